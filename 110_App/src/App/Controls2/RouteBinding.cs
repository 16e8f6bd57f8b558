/*
 * Wraps a filter expression in a table-link condition. Each binding registers itself with its
 * registry when it is built. Convert then produces a WrappedCondition that carries the registry's
 * item, this node's aliases, its name as the alias prefix and its alias position.
 */
namespace App.Controls2 {
	using System;
	using App.Adapters;
	using App.Storage;
	using Reporting;

	/// <summary>
	/// Маршрутный элемент, оборачивающий выражение в условие связи таблиц.
	/// </summary>
	[Serializable()]
	public class RouteBinding : ListNode, App.CreditorDemands.IValueConverter2
	{
		/// <summary>Реестр, в котором зарегистрирован элемент</summary>
		protected SchemaTree Registry;
		/// <summary>Номер псевдонима таблицы</summary>
		protected int Position = -1;

		/// <summary>Конструктор.</summary>
		public RouteBinding (SchemaTree registry, SchemaTree owner, string name, string alias1)
			: base (name, new string[] {alias1}, owner)
		{
			Registry = registry;
			registry.AddAttribute (this);
			// Minus one is the default position in every constructor except the one that takes a
			// position explicitly.
			Position = -1;
		}

		/// <summary>Конструктор.</summary>
		public RouteBinding (SchemaTree registry, SchemaTree owner, string name, string alias1, string alias2)
			: base (name, new string[] {alias1, alias2}, owner)
		{
			Registry = registry;
			registry.AddAttribute (this);
			Position = -1;
		}

		/// <summary>Конструктор.</summary>
		public RouteBinding (SchemaTree registry, SchemaTree owner, string name, string alias1, string alias2, string alias3)
			: base (name, new string[] {alias1, alias2, alias3}, owner)
		{
			Registry = registry;
			registry.AddAttribute (this);
			Position = -1;
		}

		/// <summary>Конструктор.</summary>
		public RouteBinding (SchemaTree registry, SchemaTree owner, string name, string alias1, string alias2, string alias3, int position)
			: base (name, new string[] {alias1, alias2, alias3}, owner)
		{
			Registry = registry;
			registry.AddAttribute (this);
			Position = position;
		}

		/// <summary>Конструктор.</summary>
		public RouteBinding (SchemaTree registry, SchemaTree owner, string name, string[] aliases)
			: base (name, aliases, owner)
		{
			Registry = registry;
			registry.AddAttribute (this);
			Position = -1;
		}

		/// <summary>
		/// Оборачивает выражение в условие связи таблиц.
		/// </summary>
		public object Convert (object value)
		{
			// Subclasses change the condition produced here by overriding CreateBinding.
			return this.CreateBinding (value);
		}

		/// <summary>
		/// Создает условие связи таблиц для выражения.
		/// </summary>
		protected virtual object CreateBinding (object value)
		{
			// The value must be an IReportBundle. Position becomes the wrapped condition's index,
			// which is passed as the alias index when the inner expression is rendered.
			return new WrappedCondition (Registry.Item (), (IReportBundle) value, this.GetAliases (), this.GetName (), Position);
		}

	}

}
