/*
 * Builds a one-line Russian description of a debtor's receivable status for action logs.
 * GetAccountsReceivableStatusText starts with a status word, then adds details read from the
 * item's string fields. Each field is skipped when it is empty, fails culture-dependent TryParse,
 * or holds a default value. AppendFormatWithSeparator joins those details with commas, relying on
 * the status word already being in the builder.
 */
#region Using Directives

using System;
using System.Text;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
#endregion

namespace GARTARO.PersonalProperty.Core.Controllers
{
	#region Вспомогательные методы расширения

	internal static class ActionLogHelperExtension
	{
		/// <summary>
		/// Puts ", " before the formatted text only when the builder already holds something, so
		/// text appended to an empty builder gets no leading comma.
		/// </summary>
		public static void AppendFormatWithSeparator(this StringBuilder sb, string format, params object[] args)
		{
			if (sb.Length > 0)
			{
				sb.Append(", ");
			}
			sb.AppendFormat(format, args);
		}

		/// <summary>
		/// Returns an empty string for any status not handled below, because the builder is then
		/// never written to.
		/// </summary>
		public static string GetAccountsReceivableStatusText(this DebtorsDebtItem debtorsDebtItem)
		{
			StringBuilder sb = new StringBuilder();
			switch (debtorsDebtItem.AccountsReceivableStatus)
			{
				case AccountsReceivableStatuses.NotPayed:
					sb.Append("Не погашено");
					break;
				case AccountsReceivableStatuses.Collected:
					sb.Append("Взыскано");
					DateTime recoveryDate;
					if (!string.IsNullOrEmpty(debtorsDebtItem.ObjectSaleDateDogovor) && DateTime.TryParse(debtorsDebtItem.ObjectSaleDateDogovor, out recoveryDate))
					{
						// A date string that parses to DateTime.MinValue is treated as unset and
						// left out.
						if (recoveryDate != default(DateTime))
						{
							sb.AppendFormatWithSeparator("Дата взыскания: {0}", recoveryDate.ToShortDateString());
						}
					}
					decimal recoveryAmount;
					if (!string.IsNullOrEmpty(debtorsDebtItem.SaleAmount) && decimal.TryParse(debtorsDebtItem.SaleAmount, out recoveryAmount))
					{
						// For 1234.5 the format yields 1,234.50 using the current culture's group
						// and decimal separators; an amount that fails to parse is omitted without
						// error.
						sb.AppendFormatWithSeparator("Сумма взыскания: {0:#,#0.00} руб.", recoveryAmount);
					}
					break;
				case AccountsReceivableStatuses.WrittenOff:
					sb.Append("Списано");
					DateTime writeOffDate;
					if (!string.IsNullOrEmpty(debtorsDebtItem.ObjectSaleDateDogovor) && DateTime.TryParse(debtorsDebtItem.ObjectSaleDateDogovor, out writeOffDate))
					{
						if (writeOffDate != default(DateTime))
						{
							sb.AppendFormatWithSeparator("Дата списания: {0}", writeOffDate.ToShortDateString());
						}
					}
					if (!string.IsNullOrEmpty(debtorsDebtItem.DocumentNumber))
					{
						sb.AppendFormatWithSeparator("Номер договора: {0}", debtorsDebtItem.DocumentNumber);
					}
					break;
				case AccountsReceivableStatuses.Sold:
					sb.Append("Продано");
					DateTime saleDate;
					if (!string.IsNullOrEmpty(debtorsDebtItem.ObjectSaleDateDogovor) && DateTime.TryParse(debtorsDebtItem.ObjectSaleDateDogovor, out saleDate))
					{
						if (saleDate != default(DateTime))
						{
							sb.AppendFormatWithSeparator("Дата продажи: {0}", saleDate.ToShortDateString());
						}
					}
					if (!string.IsNullOrEmpty(debtorsDebtItem.DocumentNumber))
					{
						sb.AppendFormatWithSeparator("Номер договора: {0}", debtorsDebtItem.DocumentNumber);
					}
					decimal saleAmount;
					if (!string.IsNullOrEmpty(debtorsDebtItem.SaleAmount) && decimal.TryParse(debtorsDebtItem.SaleAmount, out saleAmount))
					{
						sb.AppendFormatWithSeparator("Сумма продажи: {0:#,#0.00} руб.", saleAmount);
					}
					break;
				// Unlike the other cases, details here are appended with leading spaces instead of
				// commas, so the text reads as one phrase; a parsed price of zero is left out.
				case AccountsReceivableStatuses.OwnedByMortgagee:
					sb.Append("Оставлено за залоговым кредитором");
					decimal ownedByPrice;
					if (!string.IsNullOrEmpty(debtorsDebtItem.OwnedByPrice) && decimal.TryParse(debtorsDebtItem.OwnedByPrice, out ownedByPrice))
					{
						if (ownedByPrice != decimal.Zero)
						{
							sb.AppendFormat(" по цене {0:#,#0.00} руб.", ownedByPrice);
						}
					}
					if (!string.IsNullOrEmpty(debtorsDebtItem.OwnedByReason))
					{
						sb.AppendFormat(" на основании {0}", debtorsDebtItem.OwnedByReason);
					}
					break;
			}
			return sb.ToString();
		}
	}

	#endregion
}
