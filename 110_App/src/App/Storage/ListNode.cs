using System;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Data.SqlClient;
using Reporting;

namespace App.Storage
{
	#region Объект пути поиска

	/// <summary>
    /// Маршрутный элемент в структуре связных списков.
	/// </summary>
	[Serializable()]
    public class ListNode
	{
		/// <summary>
		/// Точки трассы
		/// </summary>
		internal string[] Aliases;

        /// <summary>
        /// Имя маршрутного объекта
        /// </summary>
        internal string Name;
        /// <summary>Следующий элемент списка</summary>
        internal ListNode Next;
		/// <summary>Владелец точек трассы</summary>
		internal SchemaTree Owner;

		/// <summary>
		/// Точки трассы
		/// </summary>
		public string[] GetAliases () { return this.Aliases; }

        /// <summary>
        /// Имя маршрутного объекта
        /// </summary>
        public string GetName () { return this.Name; }
		
		/// <summary>
		/// Владелец точек трассы.
		/// </summary>
		public SchemaTree GetOwner () { return this.Owner; }

		/// <summary>
		/// Конструктор.
		/// </summary>
        internal ListNode (string name, string[] aliases, SchemaTree owner)
		{
            // Next is left null, so a new node ends its list until something links it.
            // NodeEnumerator follows Next from a RouteBinding.
            Name = name;
			// The array is stored as given, not copied.
			Aliases = aliases;
		    this.Owner = owner;
		}
	}

	#endregion

}
