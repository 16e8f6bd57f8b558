using System.Xml.Serialization;
using System.Windows.Forms;
using System.Data.SqlClient;

namespace App.Storage
{
	/// <summary>
	/// Строковые константы, описывающие алгоритм проверки допустимости
	/// значений для сущности.
	/// </summary>
	public sealed class ChangeNames
	{
		#region Открытые const - Метод валидизации

		/// <summary>
		/// Алгоритм проверки допустимости значений присоединения новой сущности.
		/// </summary>
		public const string AddKind = "Add";


		/// <summary>
		/// Алгоритм проверки допустимости значений удаления сущности.
		/// </summary>
		public const string DeleteKind = "Del";

		#endregion
	}

}
