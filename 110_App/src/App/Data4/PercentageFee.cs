/*
 * Holds one fee entry for a subject, with helpers that round its Amount and that show Total as a
 * percent of BaseAmount.
 */
using System;
using System.Runtime.InteropServices;
using App.Resources;

namespace App.Data4
{
	[ComVisible(true)]
	public class PercentageFee
	{
		/// <summary>
		/// Math.Round on a decimal rounds halves to even, so 2.345 gives 2.34 and 2.355 gives 2.36.
		/// </summary>
		public decimal RoundedAmount
		{
			get
			{
				return Math.Round(Amount, 2);
			}
		}

		/// <summary>
		/// The date argument is not stored.
		/// </summary>
		public PercentageFee(Guid subjectId, decimal baseAmount, DateTime date)
		{
			SubjectId = subjectId;
			BaseAmount = baseAmount;
		}

		public PercentageFee(Guid subjectId, string surname, string givenName, byte partNumber, byte partCount, DateTime dueDate, string comment)
		{
			SubjectId = subjectId;
			Surname = surname;
			GivenName = givenName;
			PartNumber = partNumber;
			PartCount = partCount;
			DueDate = dueDate;
			Comment = comment;
		}

		/// <summary>
		/// For example, an Amount of 250 with a percent of 12 gives 30. The value is computed in
		/// double and then rounded to two places.
		/// </summary>
		public double ComputePercentOf(double percent)
		{
			return Math.Round(Convert.ToDouble(Amount) * (percent / 100.0), 2);
		}

		public string FormatPercent()
		{
			decimal num = this.CalculateShare();
			string text;
			// Exactly 100 uses the CachedString901 format, and every other share uses avs.
			if (decimal.Compare(num, 100m) == 0)
			{
				text = string.Format(StringTable.CachedString901(), num);
			}
			else
			{
				text = string.Format(StringTable.avs(), num);
			}
			return text;
		}

		/// <summary>
		/// A zero BaseAmount reports 100. Otherwise Total is divided by one percent of BaseAmount
		/// and truncated toward zero to two places. For example, BaseAmount 300 and Total 100 give
		/// 33.333…, then 3333.33 is floored to 3333, giving 33.33.
		/// </summary>
		private decimal CalculateShare()
		{
			decimal result;
			if (decimal.Compare(BaseAmount, 0m) == 0)
			{
				result = 100m;
			}
			else
			{
				decimal num = decimal.Divide(BaseAmount, 100m);
				decimal num2 = decimal.Divide(Total, num);
				result = new decimal(Convert.ToDouble(decimal.Multiply(new decimal(Math.Sign(num2)), Math.Floor(decimal.Multiply(Math.Abs(num2), 100m)))) / 100.0);
			}
			return result;
		}

		public Guid SubjectId;

		public string Surname;

		public string GivenName;

		public decimal BaseAmount;

		public decimal Amount;

		public byte PartNumber;

		public byte PartCount;

		public decimal Total;

		public int Precision = 0;

		public DateTime DueDate;

		public string Comment;
	}
}
