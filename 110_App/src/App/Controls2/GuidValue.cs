namespace App.Controls2 {
	using System;
	using App.Storage;

	/// <summary>
	/// Идентификатор, представленный значением Guid.
	/// </summary>
	[Serializable()]
	public class GuidValue : IObjectSource, System.ICloneable
	{

		/// <summary>Только конструктор</summary>
		public GuidValue (System.Guid value)
		{
			this.value = value;
		}


		public override string ToString ()
		{
			// Guid is a value type, so there is never a null value to fail on.
			return value.ToString ();
		}

		/// <summary>Клонирование</summary>
 		public object Clone ()
		{
			// The Guid is copied by value, so the clone is fully independent.
			return new GuidValue (this.value);
		}


		/// <summary>
		/// Возвращает значение.
		/// </summary>
		public object GetValue ()
		{
			return this.value;
		}

		private System.Guid value;

	}

}
