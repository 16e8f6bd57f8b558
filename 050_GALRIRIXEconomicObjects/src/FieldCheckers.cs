using System.Security.Cryptography;
using System.Collections;

namespace GALRIRIX.Economic.Objects
{
	#region Проверка длины полей
	/// <summary>
	/// Класс для проверки ограничений на длину полей
	/// </summary>
	public class FieldChecker_base
	{
		#region Verify single fields
		/// <summary>
		/// Обрезает текст до максимальной длины и запоминает имя обрезанного поля
		/// </summary>
		protected static string FixLengthField(string text, string name, int MaxLength, ref ArrayList cut_fields)
		{
			// A null text comes back as an empty string and is not recorded as a cut field.
			if( text == null ) return string.Empty;
			// A text exactly MaxLength long is kept whole and not recorded.
			if( text.Length <= MaxLength ) return text;

			// The list is created only when the first field is cut, so callers get null back if
			// nothing was trimmed.
			if(cut_fields == null) cut_fields = new ArrayList();
			cut_fields.Add(name);

			// Keeps the first MaxLength characters; for example "abcdef" with MaxLength 4 becomes
			// "abcd".
			return text.Remove(MaxLength, text.Length - MaxLength);
		}

		#endregion
	}



	/// <summary>
	/// Класс для проверки ограничений на длину полей
	/// </summary>
	public class LengthFieldsChecker: FieldChecker_base
	{
		#region Методы - свойства - конструкторы
		#region конструкторы статические - фабрики
		/// <summary>
		/// Создает класс для проверки сущностей, импортируемых из PEPro
		/// </summary>
		public static LengthFieldsChecker CreateForPePro()
		{
			// Each call returns a new checker instance.
			return new LengthFieldsChecker();
		}
		#endregion
		#endregion

		public void Check(IObject em, ref ArrayList cut_fields)
		{
        }

    }
	#endregion
}
