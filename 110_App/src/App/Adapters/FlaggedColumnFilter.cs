namespace App.Adapters {

	using System;
	using System.Xml.Serialization;
	using App.Calendar.Services;
	using App.Controls2;
	using App.Criteria;
	using App.Storage;
	using Reporting;

	#region Типы данных информера для полей таблицы

	/// <summary>
	/// Класс для детекции свойств SQL-колонки с типом bit
	/// </summary>
	[Serializable()]
	public class FlaggedColumnFilter : ColumnBase
	{
		/// <summary>
		/// Defaults to true. The deserialization constructor below restores it when the stored
		/// data holds it; otherwise a deserialized filter starts with true.
		/// </summary>
		private bool includeEmpty = true;

		#region Конструкторы

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="domain"></param>
		/// <param name="dataType">Тип поля</param>
		/// <param name="name">Имя для идентификации в контексте прикладной 
		/// программы</param>
		public FlaggedColumnFilter (SchemaTree domain, SourceInfo dataType, string name) : base (domain, dataType, name)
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
		/// исключений и имени колонки) в базе данных, которое соответствует 
		/// объекту</param>
		public FlaggedColumnFilter (SchemaTree domain, SourceInfo dataType, string name, string alias) : base (domain, dataType, name)
		{
			SetAlias (alias);
		}
		#endregion


		/// <summary>
		/// Добавлять ли к условию "или значение колонки c является пустым" в 
		/// случае, если используется матрица параметров поиска.
		/// </summary>
		public bool OwnerName ()
		{
			// Reads the empty-value flag that SetEnabled writes and CreateBuilder passes on.
			return includeEmpty;
		}

		/// <summary>
		/// Добавлять ли к условию "или значение колонки c является пустым" в 
		/// случае, если используется матрица параметров поиска.
		/// </summary>
		public void SetEnabled (bool value)
		{
			// Only builders created after this call see the new value. SearchBox instances created
			// earlier keep the value they were given.
			includeEmpty = value;
		}


		/// <summary>
		/// Создает новое выражение-аргумент.
		/// </summary>
		public override IReportBundle CreateClause ()
		{
			// The default clause checks for null and is a ListCriterion, not a ValueCriterion.
			return new ListCriterion (this, true);
		}

		/// <summary>
		/// Создает новую (а не Clone () ) секцию для WHERE.
		/// </summary>
		/// <param name="value">Не используется</param>
		public override IStatement CreateBuilder (object value)
		{
			// The argument is ignored. The builder gets the empty-value flag as it stands at this
			// moment.
			return new SearchBox (includeEmpty);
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
		public ListCriterion CreateNode (TextMatchMode operation, string value, bool checkNull)
		{
			// checkNull sets the criterion's own enabled flag and is independent of includeEmpty.
			ListCriterion result = new ListCriterion (this, checkNull);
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
		/// <param name="checkNull">Флаг для получения выражения для фильтрации на 
		/// пустое значение</param>
		/// <param name="alias">Псевдоним поля</param>
		/// <returns>Выражение для фильтрации</returns>
		public ListCriterion CreateNodeNamed (TextMatchMode operation, string value, bool checkNull, string alias)
		{
			// The alias change stays on this column and affects every criterion that refers to it.
			SetAlias (alias);
			ListCriterion result = new ListCriterion (this, checkNull);
			result.SetOperator (operation);
			result.SetText (value);
			return result;
		}


		/// <summary>
		/// Реализует конструктор для десериализации.
		/// </summary>
		protected FlaggedColumnFilter (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base (info, context)
		{
			foreach (System.Runtime.Serialization.SerializationEntry entry in info)
			{
				if (entry.Name == "FlaggedColumnFilter.includeEmpty")
					includeEmpty = (bool) entry.Value;
			}
		}

		/// <summary>
		/// Сохраняет данные для сериализации.
		/// </summary>
		public override void GetObjectData (System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue ("FlaggedColumnFilter.includeEmpty", includeEmpty);
		}

	}
	#endregion

}
