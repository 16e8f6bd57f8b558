namespace App.Criteria {
	using System;
	using System.Xml.Serialization;
	using System.Collections;
	using System.Data;
	using System.Data.SqlClient;
	using System.Runtime.Serialization;
	using App.Adapters;
	using App.Builders;
	using App.Calendar.Services;
	using App.Resources;
	using App.Storage;
	using Reporting;


	/// <summary>
	/// Класс выражения-операции, сравнивающей поле со значением.
	/// </summary>
	[Serializable()]
	public class ValueCriterion : ExpressionBase, IReportPage
	{

		#region Свойства

		/// <summary>Поле, являющееся аргументом операции</summary>
		protected ColumnFilter Owner2;
		/// <summary>Операция выражения</summary>
		protected TextMatchMode Operator = TextMatchMode.StartsWith;


		/// <summary>
		/// Операция выражения
		/// </summary>
		public TextMatchMode GetOperator () {return Operator;}

		/// <summary>
		/// Операция выражения
		/// </summary>
		public void SetOperator (TextMatchMode value) {Operator = value;}

		/// <summary>
		/// Значение
		/// </summary>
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
		public override QueryNode GetSection ()
		{
			return this.Owner2;
		}

		#endregion

		#region Конструкторы

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="column">Поле таблицы. </param>
		/// <param name="checkNull">Проверять ли значение на null.</param>
		public ValueCriterion (ColumnFilter column, bool checkNull)
		{
			// checkNull becomes the base enabled flag, and Clone copies it through IsEnabled.
			Owner2 = column;
			SetEnabled (checkNull);
		}

		#endregion


		/// <summary>
		/// Формирует выражение 
		/// </summary>
		public override void Render (System.Text.StringBuilder builder)
		{
			// Shows the raw text. The operator's value format is applied only to the SQL
			// parameter.
			builder.AppendFormat (
				SqlFormatter.DisplayFormat (this.GetOperator ()),
				GetText ()
			);
		}


		/// <summary>
		/// Формирует отрывок sql-запроса, соответствующего выражению.
		/// </summary>
		/// <param name="index">Номер отдельного присутствия выражения
		/// в sql-запросе</param>
		/// <param name="sql">Текстовый буфер sql-запроса. Следует 
		/// использовать метод Append</param>
		/// <param name="configuration">Конфигурация представления объекта</param>
		/// <param name="aliasIndex">Номер псевдонима таблицы</param>
		public override void RenderSection (int index, System.Text.StringBuilder sql, ColumnRef configuration, int aliasIndex)
		{
			// Only one parameter name is passed: FullName + index, for example Name3 for index 3.
			// It must equal the name used in LoadRows and LoadMap.
			sql.AppendFormat (
				SqlFormatter.SqlFormat (this.GetOperator ()),
				this.Owner2.IndexedName (aliasIndex) + StringTable.QualifierSeparator () + this.Owner2.ShortName (),
				this.Owner2.FullName () + index.ToString ()
			);
		}

		/// <summary>Добавляет параметры sql-запроса в список.</summary>
		public override void LoadRows (int index, System.Collections.ArrayList parameters)
		{
			// The bound value is the text run through the operator's value format, not the raw
			// text.
			string str = String.Format(SqlFormatter.ValueFormat(this.GetOperator()), this.GetText());
			// This SqlParameter constructor infers the SQL type from the string value.
			parameters.Add(new System.Data.SqlClient.SqlParameter (this.Owner2.FullName () + index.ToString (), str));
		}


		/// <summary>Добавляет значения параметров sql-запроса в таблицу.</summary>
		public override void LoadMap (int index, System.Collections.Hashtable parameters)
		{
			string str = String.Format(SqlFormatter.ValueFormat(this.GetOperator()), this.GetText());
			// Hashtable.Add throws if two criteria produce the same name, so the index must differ
			// for each occurrence.
			parameters.Add(this.Owner2.FullName() + index.ToString(), str);
		}

		#region ICloneable Members

		/// <summary>Создает копию выражения.</summary>
		public override object Clone ()
		{
			// The copy shares the same column object.
			var result = new ValueCriterion(this.Owner2, this.IsEnabled ());
			result.SetOperator (GetOperator ());
			result.SetText (GetText ());
			return result;
		}

		#endregion

		#region IReportPage Members

		/// <summary>
		/// GroupFilter sets the operator and text through these members when it builds its
		/// per-column criteria.
		/// </summary>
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
			info.AddValue (StringTable.FieldKey (), this.Owner2);
			info.AddValue (StringTable.OperatorKey (), Operator);
			info.AddValue (StringTable.TextKey (), Text);
		}


		/// <summary>
		/// Создает экземпляр класса, инициализируя значения членов по данным
		/// сериализации.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		protected ValueCriterion (SerializationInfo info, StreamingContext context)
			: base (info, context)
		{
			this.Owner2 = (ColumnFilter) info.GetValue (StringTable.FieldKey (), typeof (ColumnFilter));
			// Operator is parsed by member name, so renaming a TextMatchMode member breaks saved
			// data.
			this.Operator = (TextMatchMode) Enum.Parse (typeof (TextMatchMode), info.GetString (StringTable.OperatorKey ()));
			this.Text = info.GetString (StringTable.TextKey ());
		}

		#endregion

	}

}
