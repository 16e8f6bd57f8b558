/*
 * Field keyed 'S' that hands the raw text to the target's IMarkable.Marker.
 */
using App.Import2;
using App.Resources;

namespace App.Controls
{
	/// <summary>[Примитивная нода] Телефон</summary>
	public class PhoneField : global::App.Import2.ITextDocument
	{
		public const string PhoneLabel = "Телефон";

		public string Finish()
		{
			return StringTable.BXD();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BxL();
		}

		public char GetProcessedCount()
		{
			return 'S';
		}

		/// <summary>
		/// Unlike the other fields, this Apply has no StringTable.ao() check, so every value
		/// reaches Marker.
		/// </summary>
		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            (target as global::App.Binding.IMarkable).Marker(text);
		}

		public static PhoneField Instance = new PhoneField();
	}
}
