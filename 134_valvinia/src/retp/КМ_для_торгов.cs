/*
 * Builds Russian parenthetical status notes for debt rows and property items by reading flags and
 * amounts from dynamic rows. Each public-facing chain calls a second helper and concatenates the
 * results in a fixed order: the not-included note, then the zero-value note, then the
 * fully-recovered note for debts; mortgagee then write-off, and sold then excluded, for items.
 */
namespace valvinia.retp {
  using System;
  using System.Collections.Generic;

  using static System.Convert;

  public partial class КМ_для_торгов {

    private static string полностью_взыскана_сумма_долга (dynamic debtRow) {
      if (!debtRow.is_sale_paid) return String.Empty;
      return " (полностью взыскана сумма долга)";
    }

    private static string нулевая_стоимость_дебиторки (dynamic debtRow) {
      var debitorSum = 0M;
      // The row must be a dictionary-backed dynamic object; any other type fails this cast at
      // runtime.
      var dictDebtRow = (IDictionary<string, object>)debtRow;
      // Plain objects act as "absent" markers: they pass none of the type checks below, so missing
      // keys add nothing to the sum.
      dynamic summ = new Object();
      dynamic exactsumm = new Object();
      dynamic sumDebited = new Object(); // 💰сумма_списания
      dynamic sumExacted = new Object(); // 💰сумма_взыскания
      dynamic repaid_debtor = new Object(); // 💰погашено_должником
      if (dictDebtRow.ContainsKey("summ"))
        dictDebtRow.TryGetValue("summ", out summ);
      if (dictDebtRow.ContainsKey("exactsumm"))
        dictDebtRow.TryGetValue("exactsumm", out exactsumm);
      if (dictDebtRow.ContainsKey("sum_debited"))
        dictDebtRow.TryGetValue("sum_debited", out sumDebited);
      if (dictDebtRow.ContainsKey("sum_exacted"))
        dictDebtRow.TryGetValue("sum_exacted", out sumExacted);
      if (dictDebtRow.ContainsKey("sum_repaid_debtor"))
        dictDebtRow.TryGetValue("sum_repaid_debtor", out repaid_debtor);
      // Only string, int or double values count; other numeric types are skipped. Example: summ
      // 1000, exactsumm 400 and sum_repaid_debtor "600" leave 0, which triggers the zero-value
      // note.
      if (summ is String || summ is int || summ is double) if (summ != null) debitorSum += ToDecimal(summ);
      if (exactsumm is String || exactsumm is int || exactsumm is double) if (exactsumm != null) debitorSum -= ToDecimal(exactsumm);
      if (sumDebited is String || sumDebited is int || sumDebited is double) if (sumDebited != null) debitorSum -= ToDecimal(sumDebited);
      if (sumExacted is String || sumExacted is int || sumExacted is double) if (sumExacted != null) debitorSum -= ToDecimal(sumExacted);
      if (repaid_debtor is String || repaid_debtor is int || repaid_debtor is double) if (repaid_debtor != null) debitorSum -= ToDecimal(repaid_debtor);
      // Negative remainders also produce the zero-value note.
      return "" + (debitorSum <= 0
                    ? " (текущая стоимость 0 рублей)"
                    : String.Empty)
                + полностью_взыскана_сумма_долга(debtRow);
    }

    private static string не_включен_в_КМ(dynamic debtRow) {
      return "" + (!debtRow.not_included ? "" : " (не включен в конкурсную массу)")
                + нулевая_стоимость_дебиторки(debtRow);
    }

    private static string списан_ли_объект(dynamic item) {
      if (!item.is_write_off) return String.Empty;
      return " (списан)";
    }

    private static string оставлен_ли_за_залоговым_кредитором(dynamic item) {
      return "" + (!item.owned_by_mortgagee ? "" : " (оставлен за залоговым кредитором)")
                + списан_ли_объект(item);
    }

    private static string исключен_ли_объект(dynamic item) {
      if (!item.item_exclude) return String.Empty;
      return " (объект исключен из конкурсной массы)";
    }

    private static string продан_ли_объект(dynamic item) {
      return "" + (!item.item_sold ? "" : " (объект продан)")
                + исключен_ли_объект(item);
    }

    /// <summary>
    /// Groups thousands and always shows two decimals using the current culture, e.g. 1234567.5
    /// gives "1,234,567.50" under an English culture.
    /// </summary>
    private static string FormatCurrency(in double value) => $"{value:#,###,###,###,##0.00}";

  }
}
