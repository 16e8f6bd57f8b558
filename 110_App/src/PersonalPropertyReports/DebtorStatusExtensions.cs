/*
 * Formats text for debtor receivables reports. BuildDebtorStatus turns a DebtorsDebtItem's status,
 * and the optional string fields that go with it, into a display label. It uses AppendSeparated to
 * put each detail on a new line after the label.
 */
using System;
using System.Data.Common;
using System.Linq;
using System.Text;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace PersonalPropertyReports
{
    /// <summary>
    /// Представляет объект внутренних расширений
    /// </summary>
    internal static class DebtorStatusExtensions
    {
        /// <summary>
        /// Форматированный вывод в StringBuilder
        /// </summary>
        public static void AppendSeparated(this StringBuilder builder, string format, params object[] args)
        {
            // A line break is inserted only when something is already in the builder, so the first
            // piece has no leading newline. In BuildDebtorStatus the label always comes first, so
            // each detail lands on its own line.
            if (builder.Length > 0)
            {
                builder.Append(Environment.NewLine);
            }
            builder.AppendFormat(format, args);
        }

        /// <summary>
        /// Возвращает отображаемый статус дебиторки
        /// </summary>
        /// <param name="item">Дебиторская задолженность</param>
        /// <returns>Отображаемый статус дебиторки</returns>
        public static string BuildDebtorStatus(this DebtorsDebtItem item)
        {
            var sb = new StringBuilder();
            // A status with no case below gives an empty string.
            switch (item.AccountsReceivableStatus)
            {
                case AccountsReceivableStatuses.NotPayed:
                    sb.Append(string.Format("Действующая"));
                    break;

                case AccountsReceivableStatuses.Collected:
                    sb.Append(string.Format("Возмещена должником"));

                    if (!string.IsNullOrEmpty(item.ObjectSaleDateDogovor))
                    {
                        DateTime objDate;
                        // The date text is parsed with the current culture. Unparsable text, and a
                        // value equal to default(DateTime), are skipped silently rather than
                        // reported.
                        if (DateTime.TryParse(item.ObjectSaleDateDogovor, out objDate) && objDate != default(DateTime))
                        {
                            sb.AppendSeparated("(дата выполнения: {0})", objDate.ToShortDateString());
                        }
                    }

                    if (!string.IsNullOrEmpty(item.SaleAmount))
                    {
                        decimal saleAmount;
                        // The amount is parsed and then printed again with the current culture's
                        // number format. For example, SaleAmount "1500" gives "Возмещена
                        // должником", a newline, then "- 1500 руб.".
                        if (decimal.TryParse(item.SaleAmount, out saleAmount))
                        {
                            sb.AppendSeparated("- {0} руб.", saleAmount);
                        }
                    }
                    break;

                case AccountsReceivableStatuses.WrittenOff:
                    sb.Append(string.Format("Списана"));

                    if (!string.IsNullOrEmpty(item.ObjectSaleDateDogovor))
                    {
                        DateTime objDate;
                        if (DateTime.TryParse(item.ObjectSaleDateDogovor, out objDate) && objDate != default(DateTime))
                        {
                            sb.AppendSeparated("(дата списания {0})", objDate.ToShortDateString());
                        }
                    }

                    if (!string.IsNullOrEmpty(item.DocumentNumber))
                    {
                        sb.AppendSeparated("акт {0}", item.DocumentNumber);
                    }
                    break;

                case AccountsReceivableStatuses.Sold:
                    // For a sold debt, the contract date, act number and sale price each go on
                    // their own line, in that order, when present and parseable.
                    sb.Append(string.Format("Продана"));

                    if (!string.IsNullOrEmpty(item.ObjectSaleDateDogovor))
                    {
                        DateTime objDate;
                        if (DateTime.TryParse(item.ObjectSaleDateDogovor, out objDate) && objDate != default(DateTime))
                        {
                            sb.AppendSeparated("(договор от {0}, ", objDate.ToShortDateString());
                        }
                    }

                    if (!string.IsNullOrEmpty(item.DocumentNumber))
                    {
                        sb.AppendSeparated("акт {0}", item.DocumentNumber);
                    }


                    if (!string.IsNullOrEmpty(item.SaleAmount))
                    {
                        decimal saleAmount;
                        if (decimal.TryParse(item.SaleAmount, out saleAmount))
                        {
                            sb.AppendSeparated("цена продажи {0} руб.", saleAmount);
                        }
                    }
                    break;

                case AccountsReceivableStatuses.OwnedByMortgagee:
                    sb.Append(string.Format("Принято залогодержателем"));
                    decimal ownedByPrice;
                    // The price is shown only when it parses and is not zero. For example,
                    // OwnedByPrice "0" adds nothing.
                    if (!string.IsNullOrEmpty(item.OwnedByPrice) && decimal.TryParse(item.OwnedByPrice, out ownedByPrice))
                    {
                        if (ownedByPrice != 0)
                            sb.AppendFormat("(Цена: {0} руб.)", ownedByPrice);
                    }
                    if (!string.IsNullOrEmpty(item.OwnedByReason))
                    {
                        // The reason is also appended on the same line, straight after the label
                        // or the price.
                        sb.AppendFormat("Основание: {0}", item.OwnedByReason);
                    }
                    break;
            }

            return sb.ToString();
        }

    }
}
