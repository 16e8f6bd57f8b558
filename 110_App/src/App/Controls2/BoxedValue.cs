namespace App.Controls2 {
	using System;
	using App.Storage;

	/// <summary>
	/// Класс для указания номера в списке сущностей
	/// </summary>
	[Serializable()]
	public class BoxedValue : IObjectSource, System.ICloneable
	{

		/// <summary>
		/// Только конструктор
		/// </summary>
		public BoxedValue (object value)
		{
			this.value = value;
		}


		public override string ToString ()
		{
			// Throws NullReferenceException when the wrapped value is null.
			return value.ToString ();
		}

		/// <summary>
		/// Клонирование
		/// </summary>
 		public object Clone ()
		{
			// The copy is shallow: it wraps the same object.
			return new BoxedValue (this.value);
		}


		/// <summary>
		/// Возвращает значение.
		/// </summary>
		public object GetValue ()
		{
			return this.value;
		}

		private object value;

	}

}
