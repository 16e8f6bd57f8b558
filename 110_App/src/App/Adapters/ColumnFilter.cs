namespace App.Adapters {

	using System;
	using System.Xml.Serialization;
	using App.Calendar.Services;
	using App.Controls2;
	using App.Criteria;
	using App.Storage;
	using Reporting;

	/// <summary>
	/// Поле таблицы, отбираемое по текстовому значению.
	/// </summary>
	[Serializable()]
	public class ColumnFilter : ColumnBase
	{

		#region Конструкторы

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="domain"></param>
		/// <param name="dataType">Тип поля</param>
		/// <param name="name">Имя для идентификации в контексте прикладной 
		/// программы</param>
		public ColumnFilter (SchemaTree domain, SourceInfo dataType, string name)
			: base (domain, dataType, name)
		{
		}

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="domain"></param>
		/// <param name="dataType">Тип поля</param>
		/// <param name="name">Имя для идентификации в контексте прикладной 
		/// программы</param>
		/// <param name="alias">Имя колонки (или имя исключения или комбинация 
		/// исключений и имени колонки) в базе данных, которое 
		/// соответствует объекту</param>
		public ColumnFilter (SchemaTree domain, SourceInfo dataType, string name, string alias)
			: base (domain, dataType, name)
		{
			// Unlike the three-argument constructor, this one sets the alias right away.
			SetAlias (alias);
		}
		#endregion

		/// <summary>
		/// Создает новое выражение - аргумент.
		/// </summary>
		public override IReportBundle CreateClause ()
		{
			// A clause created here checks for null by default. Use CreateNode to choose
			// otherwise.
			return new ValueCriterion (this, true);
		}


		/// <summary>
		/// Создает новую (а не Clone () ) секцию для WHERE.
		/// </summary>
		/// <param name="value">Не используется</param>
		public override IStatement CreateBuilder (object value)
		{
			// The argument is ignored, and no empty-value flag is passed, unlike in
			// FlaggedColumnFilter.
			return new SearchBox ();
		}


		/// <summary>
		/// Получает выражение для фильтрации с указанной 
		/// операцией
		/// </summary>
		/// <param name="operation">Операция выражения</param>
		/// <param name="value">Заданное значение, которое является 
		/// фильтром данного выражения</param>
		/// <param name="checkNull">Флаг для получения выражения для фильтрации на пустое
		/// значение</param>
		/// <returns>Фильтр для данного класса</returns>
		public ValueCriterion CreateNode (TextMatchMode operation, string value, bool checkNull)
		{
			// The criterion keeps a reference to this column, so later changes to the column's
			// alias show in its SQL.
			ValueCriterion result = new ValueCriterion (this, checkNull);
			result.SetOperator (operation);
			result.SetText (value);
			return result;
		}


		/// <summary>
		/// Получает выражение для фильтрации для указанной 
		/// величины
		/// </summary>
		/// <param name="operation">Операция выражения</param>
		/// <param name="value">Заданное значение</param>
		/// <param name="checkNull">Флаг для получения выражения для фильтрации на пустое
		/// значение</param>
		/// <param name="alias">Псевдоним поля</param>
		/// <returns>Выражение для фильтрации</returns>
		public ValueCriterion CreateNodeNamed (TextMatchMode operation, string value, bool checkNull, string alias)
		{
			// SetAlias changes this shared column, not just the new criterion. Every criterion
			// already built on this column sees the new alias too.
			SetAlias (alias);
			ValueCriterion result = new ValueCriterion (this, checkNull);
			result.SetOperator (operation);
			result.SetText (value);
			return result;
		}


		/// <summary>
		/// Реализует конструктор для десериализации.
		/// </summary>
		protected ColumnFilter (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base (info, context)
		{
		}

	}

}
