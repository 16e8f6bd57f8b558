using System;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
	/// <summary>
	/// Претензия
	/// </summary>
	public class Претензия
	{
		/// <summary>
		/// The flags and dates are independent: nothing here stops a reply date with Ответ_получен
		/// false, so readers should check both.
		/// </summary>
		bool отправлена;
		bool ответ_получен;
		/// <summary>
		/// Nullable so that an unsent claim has no date instead of DateTime.MinValue.
		/// </summary>
		Nullable<DateTime> дата_отправки;
		Nullable<DateTime> дата_получения_ответа;
		/// <summary>
		/// A double holds the confirmed amount, unlike the string amounts elsewhere; rounding for
		/// display is left to the caller.
		/// </summary>
		double подтвержденная_сумма;
		string примечания;

		/// <summary>
		/// Претензия, pretsTrebDolgA, создана, если = true
		/// </summary>
		public bool Отправлена { get => отправлена; set => отправлена = value; }

		/// <summary>
		/// Реквизиты, pretsTrebDolgOtvetIs checkbox ответ на претензию получен
		/// </summary>
		public bool Ответ_получен { get => ответ_получен; set => ответ_получен = value; }

		/// <summary>
		/// Дата отправки, pretsDateoOutA дата отправки претензии
		/// </summary>
		public Nullable<DateTime> Дата_отправки { get => дата_отправки; set => дата_отправки = value; }

		/// <summary>
		/// Дата получения ответа, pretdateAnswerReceived
		/// </summary>
		public Nullable<DateTime> Дата_получения_ответа { get => дата_получения_ответа; set => дата_получения_ответа = value; }

		/// <summary>
		/// Подтвержденная сумма, pretVerifiedSum
		/// </summary>
		public double Подтвержденная_сумма { get => подтвержденная_сумма; set => подтвержденная_сумма = value; }

		/// <summary>
		/// Комментарии, pretComments
		/// </summary>
		public string Примечания { get => примечания; set => примечания = value; }
	}
}
