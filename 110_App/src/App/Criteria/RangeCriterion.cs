namespace App.Criteria {

	using System;
	using System.Collections;
	using System.Data.SqlClient;
	using App.Builders;
	using App.Calendar.Services;
	using App.Controls2;
	using App.Resources;
	using App.Storage;
	using Reporting;


	/// <summary>
	/// Выражение, представляющее собой диапазон
	/// </summary>
	[Serializable()]
	public class RangeCriterion : ExpressionBase
	{

		/// <summary>Поле, являющееся аргументом выражения</summary>
		protected NumericColumn Context;
		/// <summary>Операция выражения</summary>
		public CompareOperator Kind;
		/// <summary>Нижняя граница, если операция - between, меньше, 
		/// меньше или равно</summary>
		public decimal MinValue;
		/// <summary>Верхняя граница, если операция - between, больше, 
		/// больше или равно</summary>
		public decimal MaxValue;


		/// <summary>
		/// Поле запроса, являющегося аргументом выражения
		/// </summary>
		public override QueryNode GetSection()
		{
			return this.Context;
		}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="column">Числовое поле.</param>
		/// <param name="checkNull">Проверять ли значение на null. true 
		/// способствует созданию подходящей проверки для полей без значения</param>
		public RangeCriterion(NumericColumn column, bool checkNull)
		{
			// The column is kept by reference. Clone passes the same column object on rather than
			// copying it.
			this.Context = column;
			// checkNull is stored as the base enabled flag, which Clone reads back through
			// IsEnabled.
			SetEnabled(checkNull);
		}


		#region Формирование выражения

		/// <summary>
		/// Формирует выражение 
		/// </summary>
		public override void Render (System.Text.StringBuilder builder)
		{
			// Both bounds are always passed, and the display format for Kind decides which
			// placeholders appear. decimal.ToString uses the current culture, so the decimal
			// separator in the text follows the user's settings.
			builder.AppendFormat (
				SqlFormatter.DisplayFormat (this.Kind),
				this.MinValue.ToString (),
				this.MaxValue.ToString ()
			);
		}

		#endregion

		#region Формирование SQL-запроса

		/// <summary>
		/// Формирует отрывок sql-запроса, соответствующего выражению.
		/// </summary>
		/// <param name="index">Номер отдельного присутствия выражения в sql-запросе</param>
		/// <param name="sql">Текстовый буфер sql-запроса. Следует 
		/// использовать метод Append</param>
		/// <param name="configuration">Конфигурация представления объекта</param>
		/// <param name="aliasIndex">Номер псевдонима таблицы</param>
		public override void RenderSection (int index, System.Text.StringBuilder sql, ColumnRef configuration, int aliasIndex)
		{
			// The format gets three arguments: the qualified column, the lower parameter name and
			// the upper parameter name. A name is FullName + index + suffix. For example, FullName
			// Sum with index 2 gives Sum2 plus the lower or upper suffix. These names must match
			// the ones built in LoadRows and LoadMap.
			sql.AppendFormat (
				SqlFormatter.SqlFormat (this.Kind),
				((ColumnBase)this.Context).IndexedName (aliasIndex) + StringTable.QualifierSeparator () + this.Context.ShortName (),
				this.Context.FullName () + index.ToString () + StringTable.LowerSuffix (),
				this.Context.FullName () + index.ToString () + StringTable.UpperSuffix ()
			);
		}

		/// <summary>Добавляет параметры sql-запроса в список.</summary>
		public override void LoadRows (int index, System.Collections.ArrayList parameters)
		{
			// The lower parameter is added whatever Kind is, so every SQL format can reference it.
			// Its SQL type comes from the column's source.
			parameters.Add (new System.Data.SqlClient.SqlParameter () { ParameterName = this.Context.FullName () + index.ToString () + StringTable.LowerSuffix (), SqlValue = this.MinValue, Value = this.MinValue, SqlDbType = this.Context.Source.GetSqlDbType () });

			// Only Range adds the upper parameter. A format for any other Kind must not reference
			// the upper name, or the query has an unbound parameter.
			if (this.Kind == CompareOperator.Range)
				parameters.Add (new System.Data.SqlClient.SqlParameter () { ParameterName = this.Context.FullName () + index.ToString () + StringTable.UpperSuffix (), SqlValue = this.MaxValue, Value = this.MaxValue, SqlDbType = this.Context.Source.GetSqlDbType () });
		}

		/// <summary>Добавляет значения параметров sql-запроса в таблицу.</summary>
		public override void LoadMap (int index, System.Collections.Hashtable parameters)
		{
			// Hashtable.Add throws on a duplicate key, so each occurrence of the same column in
			// one query needs a distinct index.
			parameters.Add (this.Context.FullName () + index.ToString () + StringTable.LowerSuffix (), this.MinValue);

			if (this.Kind == CompareOperator.Range)
				parameters.Add (this.Context.FullName () + index.ToString () + StringTable.UpperSuffix (), this.MaxValue);
		}


		#endregion

		#region ICloneable Members

		/// <summary>Создает копию выражения.</summary>
		public override object Clone ()
		{
			var result = new RangeCriterion (Context, IsEnabled ());
			result.Kind = this.Kind;
			result.MinValue = this.MinValue;
			result.MaxValue = this.MaxValue;
			return result;
		}
		#endregion

		#region ISerializable Members

		/// <summary>
		/// Реализует интерфейс ISerializable и вызывается при сериализации объекта.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта. </param>
		/// <param name="context">Место назначения для данной сериализации. </param>
		public override void GetObjectData (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue (StringTable.FieldKey (), Context);
			info.AddValue (StringTable.KindKey (), Kind);
			info.AddValue (StringTable.MinValueKey (), MinValue);
			info.AddValue (StringTable.MaxValueKey (), MaxValue);
		}


		/// <summary>
		/// Создает экземпляр класса, инициализируя значения членов по данным
		/// сериализации.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта. </param>
		/// <param name="context">Место назначения для данной сериализации. </param>
		protected RangeCriterion (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base (info, context)
		{
			this.Context = (NumericColumn) info.GetValue (StringTable.FieldKey (), typeof (NumericColumn));
			// Kind is read as a string and parsed by member name, so renaming a CompareOperator
			// member breaks reading saved data.
			this.Kind = (CompareOperator) Enum.Parse (typeof (CompareOperator), info.GetString (StringTable.KindKey ()));
			this.MinValue = info.GetDecimal (StringTable.MinValueKey ());
			this.MaxValue = info.GetDecimal (StringTable.MaxValueKey ());
		}

		#endregion

	}

}
