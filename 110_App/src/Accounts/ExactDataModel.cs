/*
 * Holds the JSON models for deductions tied to a payment record, and converts between them and
 * data-set rows. TransactionDeductions gathers ExactItem entries built from transaction rows, plus
 * any part of the rate those rows leave uncovered. DeductionSummary lists DeductionItem amounts
 * read from a payment's Source text. LinkTransactions sets m and N on rows, which are two of the
 * three conditions BuildFromPayments filters on. Rows linked with a payment's RecordId are
 * therefore picked up by a later build for that payment, as long as their aP() is false.
 */
using Newtonsoft.Json;
using System.Collections.Generic;
using System.Linq;
using System;

namespace Accounts {
	public class TransactionDeductions {
		[JsonProperty( "exactList" )]
		public List<ExactItem> ExactItems {
			get => exactItems;
			set => exactItems = value;
		}
		[JsonProperty( "totalAmount" )]
		public double TotalAmount => ExactItems.Sum(p => p.Amount) + ExactSumWithoutTransaction;
		private double exactSumWithoutTransaction;
		[JsonProperty( "exactSumWithoutTransaction" )]
		public double ExactSumWithoutTransaction {
			get => exactSumWithoutTransaction;
			set => exactSumWithoutTransaction = value;
		}

		[JsonIgnore]
		private List<ExactItem> exactItems = new List<ExactItem>();

		/// <summary>
		/// Null or empty text gives a fresh instance with an empty list. Any other text, whitespace
		/// included, goes to the deserializer and may throw.
		/// </summary>
		public static TransactionDeductions FromJson(string json) {
			if (!string.IsNullOrEmpty(json))
				return JsonConvert.DeserializeObject<TransactionDeductions>(json);
			else
				return new TransactionDeductions();
		}
		public static TransactionDeductions BuildFromPayments(global::CreditorRegistry.DebtorsDataSet.DebtorsRow payment, IEnumerable<global::DataSync.AccountDataSet.TransactionRow> transactions) {
			// A row counts only when its aP() is false, its m equals this payment's RecordId and
			// its N flag is set.
			IEnumerable<global::DataSync.AccountDataSet.TransactionRow> matching = transactions.Where(p => !p.aP() && p.m == payment.RecordId && p.N);
			// A null rate becomes 0, which turns off the remainder step below.
			double rate = payment.IsRateNull() ? 0 : payment.Rate;

			TransactionDeductions result = new TransactionDeductions();
			double total = 0;
			foreach (global::DataSync.AccountDataSet.TransactionRow transaction in matching) {
				ExactItem item = new ExactItem();

				// When aG() is true the date stays null.
				if(!transaction.aG())
					item.ExactDate = transaction.I;

				item.Amount = (double)transaction.Fee;
				item.TransactionId = transaction.TransactionId;

				total += item.Amount;

				result.ExactItems.Add(item);
			}

			// The remainder is recorded only when the rate is positive and exceeds the matched
			// fees. For rate 1000 and fees 300 and 200 it is 500, so TotalAmount equals the rate.
			// For fees totalling 1200 it stays 0 and TotalAmount is 1200.
			if (rate > 0 && rate > total)
				result.ExactSumWithoutTransaction = rate - total;

			return result;
		}
	}

	public static class DeductionExtensions
	{		
		public static string ToJson(this global::App.Data5.DeductionSummary summary) {
			return JsonConvert.SerializeObject(summary);
		}
	}

	public class DeductionItem
	{
		/// <summary>
		/// Сумма записи
		/// </summary>
		[JsonProperty( "amount" )]
		public double Amount {
			get => amount;
			set => amount = value;
		}
		private double amount;
		private string notes;
		/// <summary>
		/// Заметки к записи
		/// </summary>
		[JsonProperty( "notes" )]
		public string Notes {
			get => notes;
			set => notes = value;
		}

		/// <summary>
		/// Compares with exact double equality and ordinal string equality. A null other throws
		/// inside the try and yields false.
		/// </summary>
		public bool IsSameAs(DeductionItem other) {
			try {
				return Amount == other.Amount && Notes == other.Notes;
			} catch {
				return false;
			}
		}
	}

	public static class TransactionExtensions
	{
		public static string ToJson(this TransactionDeductions deductions) {
			return JsonConvert.SerializeObject(deductions);
		}
	}

	public class ExactItem
	{
		/// <summary>
		/// Фактическая дата выдачи
		/// </summary>
		[JsonProperty( "exactDate" )]
		[JsonConverter( typeof( global::App.DocumentScanning.JsonConverters.DateJsonConverter ) )]
		public DateTime? ExactDate {
			// The getter drops the time of day, so 14:30 on a day reads back as midnight of that
			// day. The field keeps the value exactly as set.
			get => exactDate == null ? (DateTime?)null : exactDate.Value.Date;
			set => exactDate = value;
		}
		[JsonIgnore]
		private DateTime? exactDate;
		/// <summary>
		/// Сумма фактической выдачи
		/// </summary>
		private double amount;
		[JsonProperty( "amount" )]
		public double Amount {
			get => amount;
			set => amount = value;
		}
		/// <summary>
		/// Идентификатор записи доходов-расходов кассы
		/// </summary>
		private Guid? transactionId;
		[JsonProperty( "transactionId" )]
		public Guid? TransactionId {
			get => transactionId;
			set => transactionId = value;
		}

		/// <summary>
		/// Only candidates with Selected set are copied, in their original order. Unselected ones
		/// are dropped.
		/// </summary>
		public static IEnumerable<ExactItem> FromCandidates(IEnumerable<Transaction2> candidates) {
			List<ExactItem> items = new List<ExactItem>();

			foreach (Transaction2 candidate in candidates.Where(p => p.Selected)) {
				ExactItem item = new ExactItem();
				item.ExactDate = candidate.PaymentDate;
				item.TransactionId = candidate.TransactionId;
				item.Amount = candidate.Amount;

				items.Add(item);
			}

			return items;
		}

		/// <summary>
		/// Items without a TransactionId are skipped. Each remaining id marks only the first row
		/// with that id, and ids with no matching row are ignored. The rows are changed in place.
		/// </summary>
		public static void LinkTransactions(IEnumerable<ExactItem> items, IEnumerable<global::DataSync.AccountDataSet.TransactionRow> transactions, Guid ownerId) {
			foreach (ExactItem item in items.Where(p => p.TransactionId != null)) {
				global::DataSync.AccountDataSet.TransactionRow transaction = transactions.FirstOrDefault(p => p.TransactionId == item.TransactionId);
				if(transaction != null) {
					transaction.m = ownerId;
					transaction.N = true;
				}
			}
		}
	}
}

namespace App.Data5 {
	public class DeductionSummary
	{
		/// <summary>
		/// Список вычетов по проекту
		/// </summary>
		[JsonProperty( "deductList" )]
		public List<global::Accounts.DeductionItem> Deductions {
			get => deductions;
			set => deductions = value;
		}

		/// <summary>
		/// Суммарный вычет по проекту
		/// </summary>
		[JsonProperty( "totalAmount" )]
		public double TotalAmount => Deductions.Sum(p => p.Amount);

		[JsonIgnore]
		private List<global::Accounts.DeductionItem> deductions = new List<global::Accounts.DeductionItem>();

		public DeductionSummary() { }

		public static DeductionSummary FromJson(string json) {
			if (!string.IsNullOrEmpty(json))
				return JsonConvert.DeserializeObject<DeductionSummary>(json);
			else
				return new DeductionSummary();
		}
		/// <summary>
		/// If Source parses to an empty list and Limit is positive, a single item of that amount
		/// with empty notes is added. For example, empty Source and Limit 5000 give one item of
		/// 5000 and TotalAmount 5000. A null Limit counts as 0, so nothing is added, and an
		/// existing list is never touched.
		/// </summary>
		public static DeductionSummary FromPayment(global::CreditorRegistry.DebtorsDataSet.DebtorsRow payment) {
			DeductionSummary summary = FromJson(payment.Source);

			double limit = payment.IsLimitNull() ? 0 : payment.Limit;

			if (!summary.Deductions.Any() && limit > 0)
				summary.Deductions.Add(new global::Accounts.DeductionItem() { Amount = limit, Notes = "" });

			return summary;
		}
	}
}
