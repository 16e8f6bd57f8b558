using System;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using App.Resources;
using Reporting;

namespace App.Storage
{

	#region Реляции

	/// <summary>
	/// Описание объекта любой степени сложности.
	/// </summary>
	[Serializable()]
	public abstract class QueryNode : ISerializable
	{

		#region Свойства

		/// <summary>
		/// Имя в пакете прикладной программы
		/// </summary>
		public abstract string GetName ();

		#endregion

		#region Методы

		/// <summary>
		/// Создает новое выражение для данного объекта
		/// </summary>
		public abstract IReportBundle CreateClause ();

		/// <summary>
		/// Создает новую (а не Clone () ) секцию, описывающую условие реляции
		/// </summary>
		/// <param name="value1">Первый аргумент условия реляции</param>
		public abstract IStatement CreateBuilder (object value1);

		/// <summary>
		/// В случае, если выражение отбирает объекты по иерархическому типу, 
		/// эта функция возвращает список значений, допустимых для этого поля 
		/// для того, чтобы была возможность получить допустимый фильтр. 
		/// </summary>
		/// <param name="value">Список значений, 
		/// используемых при создании допустимого фильтра перегруженных объектов. 
		/// </param>
		public abstract void AddToTable (System.Collections.Hashtable value);

		#endregion

		#region Конструкторы

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="domain"></param>
		public QueryNode (SchemaTree domain)
		{
			// The node registers itself with domain before any derived constructor body runs, so
			// the domain sees it before derived fields are set. domain must not be null.
			domain.AddChild (this);
		}
		#endregion

		#region ISerializable Members

		/// <summary>
		/// Реализует интерфейс ISerializable и вызывается при сериализации объекта.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		public virtual void GetObjectData (SerializationInfo info, StreamingContext context)
		{
			// Only Parent is written here. Derived classes add their own values after calling this
			// method.
			info.AddValue (StringTable.ParentKey (), this.Parent);
		}


		/// <summary>
		/// Создает экземпляр класса, инициализируя значения членов по данным
		/// сериализации.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		protected QueryNode (SerializationInfo info, StreamingContext context)
		{
			// This constructor does not call AddChild, so a restored node is not registered with a
			// SchemaTree.
			this.Parent = (QueryNode) info.GetValue (StringTable.ParentKey (), typeof (QueryNode));
		}

		#endregion

		internal QueryNode Parent;
	}
	#endregion

}
