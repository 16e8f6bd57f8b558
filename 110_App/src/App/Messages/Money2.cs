namespace App.Messages
{
	/// <summary>
	/// Сумма, и количество
	/// </summary>
	public  class Money2
	{
		/// <summary>
		/// Сумма.
		/// </summary>
		private decimal amount;

		/// <summary>
		/// Количество.
		/// </summary>
		private int quantity;
		#region Методы доступа

		/// <summary>
		/// Сумма.
		/// </summary>
		public decimal Amount
		{
			get { return amount; }
			set { amount = value; }
		}

		/// <summary>
		/// Количество.
		/// </summary>
		public int Quantity
		{
			get { return quantity; }
			set { quantity = value; }
		}

		#endregion
		/// <summary>
		/// Returns a new instance and leaves both operands unchanged; a null operand throws.
		/// Example: (10.5, 2) + (4.5, 1) gives (15.0, 3). Decimal overflow throws, while int
		/// overflow wraps unless the build uses checked arithmetic.
		/// </summary>
		public static Money2 operator +(Money2 left, Money2 right)
		{
			Money2 result = new Money2();
			result.Amount = left.Amount + right.Amount;
			result.Quantity = left.Quantity + right.Quantity;
			return result;
		}
	}
}
