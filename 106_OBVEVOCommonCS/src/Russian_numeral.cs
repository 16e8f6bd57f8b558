namespace OBVEVO.Common.CS
{
	/// <summary>
	/// Содержит окончания для слов класса "количественные числительные" (сутки, дни, месяца, года, объекты и т.п.).
	/// </summary>
	public class Russian_numeral
	{
		/// <summary>Создать экземпляр класса.</summary>
		/// <param name="word_1">Окончание для слов, заканчивающихся на '1'.</param>
		/// <param name="word_234">Окончание для слов, заканчивающихся на '2', '3', '4'.</param>
		/// <param name="word_other">Окончание для слов, заканчивающихся не на '1', '2', '3', '4'.</param>
		public Russian_numeral(string word_1, string word_234, string word_other)
		{
			// Each argument is the whole word form for its count group, e.g. "день", "дня",
			// "дней".
			this.word_1 = word_1;
			this.word_234 = word_234;
			this.word_other = word_other;
		}

		/// <summary>Окончание для слов, заканчивающихся на '1'.</summary>
		public string word_1;
		/// <summary>Окончание для слов, заканчивающихся на '2', '3', '4'.</summary>
		public string word_234;
		/// <summary>Окончание для слов, заканчивающихся не на '1', '2', '3', '4'.</summary>
		public string word_other;

	    /// <summary>
	    /// Подбирает по количеству его окончание
	    /// </summary>
	    public string numeral(int num)
	    {
	        // Remainders 11 to 19 take word_other whatever the last digit: 11 and 111 give "дней",
	        // but 21 gives "день". A remainder of 10 goes on to the digit check and also gets
	        // word_other.
	        if (num % 100 > 10 && num % 100 < 20)
	        {
	            return word_other;
	        }

	        // Otherwise the last digit decides: 2 → "дня", 0 or 5 → "дней". Negative numbers give
	        // negative remainders, so they always get word_other.
	        switch (num % 10)
	        {
	            case 1:
	                return word_1;
	            case 2:
	            case 3:
	            case 4:
	                return word_234;
	            default:
	            return word_other;
	        }
	    }


		/// <summary>Окончания для слов класса "количественные числительные".</summary>
		public static Russian_numeral days = new Russian_numeral(
			"день", "дня", "дней");

	    /// <summary>Окончания для слов класса "количественные числительные".</summary>
		public static Russian_numeral monthes = new Russian_numeral(
			"месяц", "месяца", "месяцев");

		/// <summary>Окончания для слов класса "количественные числительные".</summary>
		public static Russian_numeral years = new Russian_numeral(
			"год", "года", "лет");

		/// <summary>Окончания для слов класса "количественные числительные".</summary>
		public static Russian_numeral objects = new Russian_numeral(
			"объект", "объекта", "объектов");

		/// <summary>Окончания для слов класса "количественные числительные".</summary>
		public static Russian_numeral strings = new Russian_numeral(
			"строка", "строки", "строк");

		/// <summary>Окончания для слов класса "количественные числительные".</summary>
		public static Russian_numeral sendings = new Russian_numeral(
			"отправление", "отправления", "отправлений");

	}
}
