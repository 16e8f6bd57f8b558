/*
 * Holds one payment as shown in a list where it can be selected: a selection flag, the transaction
 * id, an optional date, a contact name and a decimal amount. FromPayment copies these values from
 * a TransactionRow. Selected is the flag that RepaymentExtensions.ToRepayments later filters on,
 * and each property has its own JSON key.
 */
using System;
using TransactionRow = DataSync.AccountDataSet.TransactionRow;

namespace Accounts
{
    /// <summary>
    /// Repayment historyline payment item.
    /// </summary>
    public class Transaction2
    {
        private bool selected;

        private System.Guid transactionId;

        /// <summary>
        /// Nullable, so a payment without a date keeps null; the value is written through
        /// DateJsonConverter.
        /// </summary>
        private System.Nullable<System.DateTime> paymentDate;

        private string contactName;

        private decimal amount;

        /// <summary>
        /// Indicates whether the payment is selected.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("selected")]
        public bool Selected
        {
            get
            {
                return selected;
            }

            set
            {
                selected = value;
            }
        }

        /// <summary>
        /// See <see cref="P:DataSync.AccountDataSet.TransactionRow.TransactionId"/>.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("transactionId")]
        public System.Guid TransactionId
        {
            get
            {
                return transactionId;
            }

            set
            {
                transactionId = value;
            }
        }

        /// <summary>
        /// See <see cref="P:DataSync.AccountDataSet.TransactionRow.I"/>.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("paymentDate")]
        [Newtonsoft.Json.JsonConverterAttribute(typeof(App.DocumentScanning.JsonConverters.DateJsonConverter))]
        public System.Nullable<System.DateTime> PaymentDate
        {
            get
            {
                return paymentDate;
            }

            set
            {
                paymentDate = value;
            }
        }

        /// <summary>
        /// See <see cref="P:DataSync.AccountDataSet.TransactionRow.h"/>.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("contactName")]
        public string ContactName
        {
            get
            {
                return contactName;
            }

            set
            {
                contactName = value;
            }
        }

        /// <summary>
        /// See <see cref="P:DataSync.AccountDataSet.TransactionRow.Fee"/>.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("amount")]
        public decimal Amount
        {
            get
            {
                return amount;
            }

            set
            {
                amount = value;
            }
        }

        /// <summary>
        /// isSelected defaults to false, so the lists that TransactionList builds start with
        /// nothing selected.
        /// </summary>
        public static Transaction2 FromPayment(TransactionRow transaction, bool isSelected = false)
        {
            Transaction2 result = new Transaction2();
            result.Selected = isSelected;
            result.TransactionId = transaction.TransactionId;
            if (!transaction.aG())
            {
                result.PaymentDate = transaction.I;
            }

            // When aF() is true, the name is an empty string rather than null; otherwise h is
            // copied.
            result.ContactName = (transaction.aF() ? string.Empty : transaction.h);
            // Fee is kept as a decimal here; ToRepayments converts it to double later.
            result.Amount = transaction.Fee;
            return result;
        }
    }
}
