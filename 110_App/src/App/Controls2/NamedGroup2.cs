using System;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using App.Resources;
using App.Storage;
using Reporting;

namespace App.Controls2
{

	#region Списки наследования

	/// <summary>
	/// Список реляционных условий присоединения таблиц, которые 
	/// отображают переход между объектами в иерархии наследования.
	/// </summary>
	[Serializable()]
	public class NamedGroup2 : QueryNode
	{

		/// <summary>Реляции</summary>
		public ColumnBase[] Children;
		/// <summary>Имя иерархии наследования</summary>
		private string name;


		/// <summary>
		/// Имя в пакете прикладной программы
		/// </summary>
		public override string GetName ()
		{
			return this.name;
		}


		/// <summary>
		/// Создает новую секцию для WHERE.
		/// </summary>
		/// <param name="value">Не используется</param>
		public override IStatement CreateBuilder (object value)
		{
			// The argument is ignored.
			return new SearchBox ();
		}


		/// <summary>
		/// В данной реализации метод ничего не делает.
		/// </summary>
		/// <param name="parentTypes">Список уже сформированных контекста 
		/// представителей.
		/// </param>
		public override void AddToTable (System.Collections.Hashtable parentTypes)
		{
		}


		/// <summary>
		/// The array is stored as given, not copied. GroupFilter needs at least one child and looks
		/// children up by their Source column id.
		/// </summary>
		public NamedGroup2 (SchemaTree domain, string name, ColumnBase[] children)
			:base(domain)
		{
			Children = children;
			this.name = name;
		}


		/// <summary>
		/// Shorthand for a group of exactly two columns.
		/// </summary>
		public NamedGroup2 (SchemaTree domain, string name, ColumnBase first, ColumnBase second)
			:base(domain)
		{
			Children = new ColumnBase[]{first, second};
			this.name = name;
		}


		/// <summary>
		/// Создает новое выражение для данного списка
		/// </summary>
		public override IReportBundle CreateClause ()
		{
			// The clause keeps a reference to this group, so changes to Children show in its SQL.
			return new App.Adapters.GroupFilter (this);
		}


		#region ISerializable Members

		/// <summary>
		/// Реализует интерфейс ISerializable и вызывается при сериализации объекта.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		public override void GetObjectData (SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData (info, context);
			info.AddValue (StringTable.NameKey (), this.name);
			// Children are written as ColumnBase[], and the reading constructor expects the same
			// array type.
			info.AddValue (StringTable.ChildrenKey (), this.Children);
		}


		/// <summary>
		/// Создает экземпляр класса, инициализируя значения членов по данным
		/// сериализации.
		/// </summary>
		/// <param name="info">Данные, необходимые для сериализации объекта.</param>
		/// <param name="context">Место назначения для данной сериализации.</param>
		protected NamedGroup2 (SerializationInfo info, StreamingContext context)
			: base (info, context)
		{
			this.name = info.GetString (StringTable.NameKey ());
			this.Children = (ColumnBase[]) info.GetValue (StringTable.ChildrenKey (), typeof (ColumnBase[]));
		}

		#endregion
	}

	#endregion

}
